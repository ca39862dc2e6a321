#!/bin/sh
echo "belsadex_all_reg: the client programs registered in $(pwd)" | tee -a belsadex_all_reg.log
